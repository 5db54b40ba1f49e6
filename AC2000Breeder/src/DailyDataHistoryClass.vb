Imports DalnoMex
Imports SolnoLio
Imports AC2000_Broiler

''' <summary>
''' History of one Short per growth day, kept by day number, with a running total for each day.
''' </summary>
Public Class DailyDataHistoryClass
    Inherits HistoryBaseClass

#Region "Variables"

    ''' <summary>
    ''' Keyed by growth day. Add throws on a duplicate day, and nothing here clears the list, so
    ''' reading the same days twice fails.
    ''' </summary>
    Protected m_listObjDailyData As New SortedList(Of Integer, DailyData)
    ''' <summary>
    ''' The running total carries across CopyData calls and is not reset here.
    ''' </summary>
    Protected m_intAccumulate As Integer
    Protected m_LastDayData As DailyData

#End Region

    ''' <summary>
    ''' Constructor
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub New()
        ' Each record is a single Short of 2 bytes.
        struct_size = 2
        m_intRecordSize = struct_size
    End Sub

#Region "Properties and Events"

    ''' <summary>
    ''' Sets or returns the PC table index
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Overrides Property PCTableIndex() As Long
        Get
            Return m_intCurrentPCIndex
        End Get
        Set(ByVal Value As Long)

            ' This works in bytes. For example, Value 10 gives index 8; with growth day 20, the
            ' size is 20*2 - 8 = 32 bytes, which is 16 records.
            m_intCurrentPCIndex = Value - m_intRecordSize

            m_intTotalTableDataSize = m_intGrowthDay * 2 - m_intCurrentPCIndex

            m_intTotalNofRecords = CInt(m_intTotalTableDataSize / m_intRecordSize)

            m_intOffset = m_intCurrentPCIndex

        End Set
    End Property

    ''' <summary>
    ''' Gets the data for the requested day
    ''' </summary>
    ''' <param name="Index"></param>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Default Public ReadOnly Property DataForDay(ByVal Index As Integer) As DailyData
        Get
            If m_listObjDailyData.Count > 0 Then
                ' Index is a growth day key, and a day not in the list throws. While the list is
                ' empty, m_LastDayData is returned instead.
                Return m_listObjDailyData(Index)
            Else
                Return m_LastDayData
            End If
        End Get
    End Property

    Public ReadOnly Property SumData() As Integer
        Get
            Return m_intAccumulate
        End Get
    End Property

#End Region

#Region "Methods"

    ''' <summary>
    ''' Initializes the table
    ''' </summary>
    ''' <param name="TablePreferncesSet">Table preferences object, can be null</param>
    ''' <param name="RelatedObjects">List of related objects</param>
    ''' <remarks></remarks>
    Public Overrides Sub InitializeTable(ByVal TablePreferncesSet As Object, Optional ByVal RelatedObjects As List(Of Object) = Nothing)
        MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)
        ' Here m_intCurrentPCIndex counts records. For example, growth day 30 and index 10 give 40
        ' bytes, 20 records and offset 20.
        m_intTotalTableDataSize = (m_intGrowthDay - m_intCurrentPCIndex) * m_intRecordSize
        m_intTotalNofRecords = CInt(m_intTotalTableDataSize / m_intRecordSize)

        m_intOffset = m_intCurrentPCIndex * m_intRecordSize
        m_intCurrentPCIndex = m_intOffset

    End Sub

    ''' <summary>
    ''' Copy table data from byte array to structure and vise versa
    ''' </summary>
    ''' <param name="data_direction"> data direction DataToStruct (receiving
    ''' data) , or StructToData (sending data)</param>
    ''' <remarks></remarks>
    Public Overrides Sub CopyData(ByVal data_direction As DataDirection)
        Dim index As Integer = 1
        Dim i As Integer
        Dim TempData As Short

        ' Read each one of records
        For i = 0 To m_intTotalNofRecords - 1

            m_objHistoryRecord = New DailyData

            Utilities.ElementConverter(conv_buf, TempData, data_direction, index, IsBigEndian)

            ' The index advances before the day is derived, so reading from index 0 labels the
            ' first record day 1.
            m_intCurrentPCIndex += m_intRecordSize

            ' Values are Shorts and may be negative, so the total can go down.
            m_intAccumulate += TempData

            m_objHistoryRecord.UpdateData(DailyDataMember.Data, TempData)

            ' Dividing with / yields a Double, which CShort in UpdateData rounds. Even byte
            ' indexes divide exactly.
            m_objHistoryRecord.UpdateData(DailyDataMember.GrowthDay, m_intCurrentPCIndex / m_intRecordSize)

            m_objHistoryRecord.UpdateData(DailyDataMember.DataAccumulate, m_intAccumulate)

            ' insert the record to the data
            m_listObjDailyData.Add(m_objHistoryRecord.GrowthDay, CType(m_objHistoryRecord, DailyData))

        Next

    End Sub

    Protected Overrides Sub SetLanguageColumnsNames()

    End Sub

#End Region

#Region "Structures and Enumerators"

    ''' <summary>
    ''' Structure that holds the daily data
    ''' </summary>
    ''' <remarks></remarks>
    Public Structure DailyData

        Public GrowthDay As Short
        Public Data As Short
        Public DatAccumulate As Integer

        ''' <summary>
        ''' Method to update specific member
        ''' </summary>
        ''' <param name="MemberToUpdate"></param>
        ''' <param name="value"></param>
        ''' <remarks></remarks>
        Public Sub UpdateData(ByVal MemberToUpdate As DailyDataMember, ByVal value As Object)
            Select Case MemberToUpdate

                Case DailyDataMember.GrowthDay
                    GrowthDay = CShort(value)
                Case DailyDataMember.Data
                    Data = CShort(value)
                Case DailyDataMember.DataAccumulate
                    DatAccumulate = CInt(value)
            End Select
        End Sub

    End Structure

    Public Enum DailyDataMember
        GrowthDay
        Data
        DataAccumulate
    End Enum

    Protected Enum MortalityGender
        Female
        Male
    End Enum

#End Region

End Class
