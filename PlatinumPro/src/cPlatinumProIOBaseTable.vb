' Base table for IO tables that tracks whether the user has edited the grid. The ReadData
' overloads and the transmit copy only resize buffers and report success.
' UpdateChangesMonitorTracker stores a snapshot of each row plus a changed flag. CheckChange
' compares a row's current grid values with that snapshot and updates the flag. DataHasChange
' reports whether any row is flagged, so the tracker must be filled before the other two are
' called.
Imports DalnoMex
Imports SolnoLio
Imports SolnoLio.Controller_Tables_Bytes_Size

Public Class cPlatinumProIOBaseTable : Inherits cPlatinumProTable

#Region "Class Members"
    Protected m_boolDataHasChange As Boolean
    ''' <summary>
    ''' Keyed by row number; each list holds the snapshot values of the monitored columns in order,
    ''' followed by one Boolean changed flag.
    ''' </summary>
    Protected m_objChangesMonitorTracker As New Dictionary(Of Int16, List(Of Object))
    Protected Const CHANNEL_COLUMN As Byte = 0
    Protected Const FUNC_NAME_COLUMN As Byte = 1
    Protected Const DEVICE_NUMBER_COLUMN As Byte = 2
    ''' <summary>
    ''' Position of the changed flag in each tracker list, set to the monitored column count; with 5
    ''' columns and first monitored column 1, values sit at 0 to 3 and the flag at 4.
    ''' </summary>
    Protected MONITOR_FLAG_INDEX As Byte = 2
    Protected m_intFirstDataColumnToMonitor As Byte = 1
    ''' <summary>
    ''' Maps a grid column to its position in the tracker list; it is reset for each row.
    ''' </summary>
    Protected m_intMonitorTrackerDataColumnCounter As Byte
#End Region

#Region "Class Methods"

    Public Overrides Function ReadData(ByRef buffer As Byte(), Primary As Byte, TableCommand As Byte, TableSize As UInt16,
                                       Offset As UInt16, TableVersion As DalnoMex.TableVersion) As Boolean
        ' ReDim with upper bound TableSize yields TableSize + 1 zeroed bytes; nothing is read.
        ReDim buffer(TableSize)
        Return True
    End Function

    Public Overrides Function ReadData(Primary As Byte, offset As UInt16) As Boolean
        ReDim conv_buf(m_intTotalTableDataSize)
        Return True
    End Function

    Public Overrides Function ReadData(Primary As Byte, bytes_to_read As UInt16, offset As UInt16) As Boolean
        ReDim conv_buf(bytes_to_read)
        Return True
    End Function

    Protected Overrides Sub CopyDataForReceive()

    End Sub

    Protected Overrides Sub CopyDataForTransmit()
        ' ReDim without Preserve replaces conv_buf with a zeroed array.
        ReDim conv_buf(m_intTotalTableDataSize)
    End Sub

    ''' <summary>
    ''' Dictionary.Add throws if a row key already exists, so this runs once per fresh tracker and
    ''' before any CheckChange call.
    ''' </summary>
    Protected Sub UpdateChangesMonitorTracker(dg_table As datagridTable)
        Dim change_tracker As List(Of Object)

        For row_number As Int32 = 0 To m_intTableTotalRows - 1
            change_tracker = New List(Of Object)

            m_intMonitorTrackerDataColumnCounter = 0
            For column_number As Int32 = m_intFirstDataColumnToMonitor To m_intTableTotalColumns - 1
                change_tracker.Add(dg_table(row_number, column_number))
                m_intMonitorTrackerDataColumnCounter += 1
            Next column_number
            MONITOR_FLAG_INDEX = m_intMonitorTrackerDataColumnCounter
            change_tracker.Add(False) 'The last item in the list will indicate change for that row
            m_objChangesMonitorTracker.Add(row_number, change_tracker)
        Next row_number
    End Sub

    ''' <summary>
    ''' A missing row key makes Item throw. Numeric values compare via Val, so "5" and "5.0" match;
    ''' a DBNull grid cell counts as a change only if the snapshot is not an empty string.
    ''' </summary>
    Protected Sub CheckChange(row As Int16, dg_table As datagridTable)
        Dim dg_data As List(Of Object)
        Dim data_is_changed As Boolean

        dg_data = m_objChangesMonitorTracker.Item(row)
        data_is_changed = False
        m_intMonitorTrackerDataColumnCounter = 0
        For column_number As Int32 = m_intFirstDataColumnToMonitor To m_intTableTotalColumns - 1
            If data_is_changed = True Then
                Exit For
            ElseIf IsDBNull(dg_table(CInt(row), column_number)) = False Then
                If IsDBNull(dg_data.Item(m_intMonitorTrackerDataColumnCounter)) = True Then
                    data_is_changed = True
                    Exit For
                ElseIf IsNumeric(dg_data.Item(m_intMonitorTrackerDataColumnCounter)) And IsNumeric(dg_table(CInt(row), column_number)) Then
                    If Val(dg_data.Item(m_intMonitorTrackerDataColumnCounter)) <> Val(dg_table(CInt(row), column_number)) Then
                        data_is_changed = True
                    End If
                Else
                    If dg_data.Item(m_intMonitorTrackerDataColumnCounter) <> dg_table(CInt(row), column_number) Then
                        data_is_changed = True
                    End If
                End If
            ElseIf dg_data.Item(m_intMonitorTrackerDataColumnCounter) <> "" Then
                data_is_changed = True
            End If
            m_intMonitorTrackerDataColumnCounter += 1
        Next column_number
        ' The entry is rewritten only when the flag flips.
        If dg_data.Item(MONITOR_FLAG_INDEX) <> data_is_changed Then
            m_objChangesMonitorTracker.Remove(row)
            dg_data.Item(MONITOR_FLAG_INDEX) = data_is_changed
            m_objChangesMonitorTracker.Add(row, dg_data)
        End If
    End Sub

    Protected Function DataHasChange() As Boolean
        ' FirstOrDefault returns Nothing when no row is flagged or the tracker is empty, giving
        ' False.
        If IsNothing(m_objChangesMonitorTracker.Values.FirstOrDefault(Function(x) x.Item(MONITOR_FLAG_INDEX) = True)) = True Then
            Return False
        Else
            Return True
        End If
    End Function
#End Region
End Class
