' Works out where to start reading a controller's history and how many bytes to request. It treats
' the controller's store as a ring of _DeviceDBSize records and compares the controller's record
' index with the number of records already saved. Efficiency_CalculateOffset passes in the growth
' day and the last saved day. Efficiency_CalculateOffsetAndByteToRead then writes _Offset and
' _BytesToRead, logs both, and callers read those fields afterwards.
Option Strict Off
Option Explicit On

Public class cPlatinumHistory
    inherits SolnoLio.cHistoryTable

    protected _lastDaySavedInDataBase as integer
    ''' <summary>
    ''' Default ring size in records. It is used whenever the DeviceDBSize argument is left at 0.
    ''' </summary>
    protected _DeviceDBSize as integer = 80
    protected _Offset as integer 
    protected _deleteLastRow As boolean = false

    protected _controllerGrowthDayReverseChanged as boolean  = false

    ''' <summary>
    ''' The returned 1 carries no result; the outcome is only in _Offset and _BytesToRead after the
    ''' call.
    ''' </summary>
    public overridable function Efficiency_CalculateOffset()  as integer
        dim FIXED_DAY as string = "DAY"
        try
            Efficiency_CalculateOffsetAndByteToRead(m_intGrowthDay, _lastDaySavedInDataBase)
            return 1
        catch ex as Exception
            throw
        end try
    end function

    protected overridable function Efficiency_CalculateOffsetAndByteToRead(byval CurrentControllerRecordsIndex as integer, _
                                                byVal NumberOfRecordsInDB  as Integer,  _
                                                Optional byVal DeviceDBSize as integer = 0, _
                                                optional byVal FixedDataTable as Boolean = false ) as Integer
        dim DayMultiplier As Integer
        Dim VarToSubtract as integer
        If DeviceDBSize=0 then DeviceDBSize = _DeviceDBSize

        ' DayMultiplier counts completed passes through the ring. When it is nonzero,
        ' VarToSubtract works out to index minus DeviceDBSize; for example, index 100 with size 80
        ' gives 1 and 20.
        DayMultiplier = CInt(Fix(CurrentControllerRecordsIndex / DeviceDBSize))
        VarToSubtract = 0

        If DayMultiplier <> 0 Then
            VarToSubtract = CurrentControllerRecordsIndex Mod DeviceDBSize + DeviceDBSize * (DayMultiplier - 1)
        Else
            VarToSubtract = 0
        End If

        If FixedDataTable then
            _Offset = NumberOfRecordsInDB - VarToSubtract
        else
            _Offset = NumberOfRecordsInDB - 1 - VarToSubtract
        End If

        ' Example with index 100, 95 saved and size 80: the offset is 95-1-20=74. Because a pass
        ' is complete, the byte count becomes (100-95)*struct_size. If the database holds more
        ' records than the controller, reading restarts at 0 with the whole ring, or with just the
        ' index when no pass is complete.
        If _Offset < 0 Or NumberOfRecordsInDB > CurrentControllerRecordsIndex Then
            _Offset = 0
            ' CUShort throws OverflowException when the product is negative or above 65535.
            _BytesToRead =  CUShort(DeviceDBSize * struct_size)
            If DayMultiplier = 0 Then _BytesToRead =  CUShort(CurrentControllerRecordsIndex * struct_size)
        Else
            _BytesToRead = CUShort((CurrentControllerRecordsIndex - _Offset) * struct_size)
            If DayMultiplier <> 0 Then 
                _BytesToRead = CUShort((CurrentControllerRecordsIndex - NumberOfRecordsInDB) * struct_size)
                If _BytesToRead = 0 Then _BytesToRead = CUShort(struct_size)
            End If
        End If
        DalnoMex.Utilities.WriteLoggerFile("CommNsense - History", "Efficiency_CalculateOffset", CType(m_intControllerID, Byte), m_intTableCommandID,  _
                                        vbTab & "CurrentControllerRecordsIndex = " & CurrentControllerRecordsIndex & vbNewLine & _
                                        vbTab & "Me.NumberOfRecordsInDB = " & NumberOfRecordsInDB & vbNewLine & _
                                        vbTab & "offset = " & _Offset & vbNewLine & _
                                        vbTab & "Me._bytesToRead = " & _BytesToRead, 0, True, True, "", False, False)
        return VarToSubtract
    End Function

    ''' <summary>
    ''' A history table of this family names its columns and adds its queued records itself where it
    ''' reads them through the history read process.
    ''' </summary>
    Protected Overrides Sub SetLanguageColumns()
    End Sub

    Protected Overrides Sub AddReceivedRecordToDB()
    End Sub

End class    
