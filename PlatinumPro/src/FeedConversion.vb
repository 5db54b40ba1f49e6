' Turns raw feed-conversion history records from a controller buffer into rows of a DataTable and
' sets up a grid to show them. The constructor fixes the command ID, table name, record size and
' measured columns, then creates the table. CopyData walks each block, unpacks every record's
' fields through one running buffer position and passes each record to AddReceivedRecordToDB,
' which scales the raw integers into display values. SetLanguageColumns builds the localized
' headers that PrepareGridForDisplay applies with per-column number formats.
Imports DalnoMex

Public Class FeedConversion
    Inherits cPlatinumProHistoryTable

    ''' <summary>
    ''' Field order here is the order CopyData reads from the buffer, and the structure's size
    ''' becomes the record size, so adding or reordering fields changes how every record is read.
    ''' </summary>
    Private Structure FeedConversion_Struct

        Public GrowthDay As Int16
        Public RecordIndex As UInt16
        Public BirdWeight As UInt16
        Public FeedConversion As Integer
        Public DailyFeed As UInt32

    End Structure

    Public Sub New()

        _ShowColumnsHeader = True     ' the columns names defined in the m_strListDBTableColumnsNames
        select_last_row = True
        m_intTableCommandID = &H93
        m_strTableName = "Menu_Item_43"""
        m_objHistoryRecord = New FeedConversion_Struct
        struct_size = Utilities.Sizeof(m_objHistoryRecord)
        m_intRecordSize = struct_size


        ' Only the three measured columns are listed here, although AddReceivedRecordToDB also
        ' writes GrowthDay and RecordIndex into each row.
        m_strListDBTableColumnsNames.AddRange({"BirdWeight", "DailyFeed", "FeedConversion"})
        CreateHistoryDBTable()


        Utilities.DisposeObject(m_objHistoryRecord)
    End Sub

    Public Overrides Sub CopyData(ByVal data_direction As DataDirection)
        Dim i As Integer
        Dim j As Integer

        ' i is the shared read position. It is set once before the loop and never reset, so each
        ' converter call has to advance it for consecutive records to be read back to back.
        i = 0

        For j = 0 To m_intNofRecordsInBlock - 1

            m_objHistoryRecord = New FeedConversion_Struct

            ElementConverterA(conv_buf, m_objHistoryRecord.GrowthDay, data_direction, i)
            ElementConverterA(conv_buf, m_objHistoryRecord.RecordIndex, data_direction, i)

            ElementConverterA(conv_buf, m_objHistoryRecord.BirdWeight, data_direction, i)
            ElementConverterA(conv_buf, m_objHistoryRecord.FeedConversion, data_direction, i)
            ElementConverterA(conv_buf, m_objHistoryRecord.DailyFeed, data_direction, i)

            ' The current index follows the last record read, so after the loop it holds the final
            ' record's index.
            m_intCurrentPCIndex = m_objHistoryRecord.RecordIndex
            AddReceivedRecordToDB()
            Utilities.DisposeObject(m_objHistoryRecord)
        Next
    End Sub

    Public Overrides Function PrepareGridForDisplay(ByRef dg_display As datagridDisplay) As Boolean

        Dim i1 As Integer

        For i1 = 0 To m_strListLanguageColumnsNames.Count - 1
            dg_display.TheDataGrid.Columns(i1).HeaderText = m_strListLanguageColumnsNames(i1)
            dg_display.ColumnAlignment(i1) = DataGridViewContentAlignment.MiddleCenter
        Next

        ' Column 1 gets two decimals for LB_OZ and three for any other unit.
        If Me.WeightUnit = WeightUnits.LB_OZ Then
            dg_display.ColumnFormat(1) = "{0:0.00}"
        Else
            dg_display.ColumnFormat(1) = "{0:0.000}"
        End If

        dg_display.ColumnFormat(2) = "{0:0}"
        dg_display.ColumnFormat(3) = "{0:0.00}"
        dg_display.TheDataGrid.ReadOnly = True

        Return True

    End Function

    Protected Overrides Sub SetLanguageColumns()

        m_strListLanguageColumnsNames.Clear()
        m_strKeyListLanguageColumnsNames.Clear()

        ' With the three names added in the constructor, i runs 0 to 1, so only the keys
        ' PP_P_Feed_Conversion0 and PP_P_Feed_Conversion1 are looked up.
        For i As Integer = 0 To m_strListDBTableColumnsNames.Count - 2       ' not including the record index column
            m_strListLanguageColumnsNames.Add(Language("PP_P_Feed_Conversion" + (i).ToString()))
        Next

        m_strKeyListLanguageColumnsNames.Add(m_strTableName, m_strListLanguageColumnsNames)

    End Sub

    Protected Overrides Sub AddReceivedRecordToDB()
        m_objTableRecordToAdd = m_dtObjTableDB.NewRow()
        m_objTableRecordToAdd.Item("GrowthDay") = m_objHistoryRecord.GrowthDay
        m_objTableRecordToAdd.Item("RecordIndex") = m_objHistoryRecord.RecordIndex
        m_intListAddedIndexes.Add(Val(m_objTableRecordToAdd.Item("RecordIndex")))

        ' The raw weight is divided by 1000 before unit conversion. For example, 2350 becomes
        ' 2.35.
        m_objTableRecordToAdd.Item("BirdWeight") = WeightToViewNoFormat(m_objHistoryRecord.BirdWeight / 1000)
        ' -1 marks a missing value and is stored as the localized not-available text. Any other
        ' value is divided by 10000, so 15230 becomes 1.523.
        m_objTableRecordToAdd.Item("FeedConversion") = IIf(m_objHistoryRecord.FeedConversion = -1, Language("PP_na"), m_objHistoryRecord.FeedConversion / 10000)

        ' The raw feed is divided by 10, converted to the view unit, rounded to no decimals and
        ' truncated. For example, 12345 becomes 1234.5 before conversion and rounding.
        m_objTableRecordToAdd.Item("DailyFeed") = Fix(RoundNumber(WeightToViewNoFormat(m_objHistoryRecord.DailyFeed / 10), 0))
        m_dtObjTableDB.Rows.Add(m_objTableRecordToAdd)
        Utilities.DisposeObject(m_objTableRecordToAdd)
    End Sub

    ''' <summary>
    ''' The body is empty, so this class replaces the base save step with nothing.
    ''' </summary>
    Protected Overrides Sub SaveHistoryTableDatabase()

    End Sub


End Class
