''' <summary>
''' Keeps scale history for five device groups (Female_1, Male_1, Female_2, Male_2 and Common)
''' inside one ScaleMixedHistoryData value. Each group has its own list of ScaleHistory_Struct
''' records and its own byte buffer. Every method uses a Select Case on a Mixed_Devices value to
''' pick the matching list or buffer, so each operation touches exactly one group. The list methods
''' call members on the lists directly, so the lists must exist before Clear, AddItem, RemoveItem,
''' GetItem or the count is used. Nothing ties a group's list to its buffer; the buffer methods only
''' read, replace or reallocate the array.
''' </summary>
Friend Structure ScaleMixed_History
    Public scaleData As ScaleMixedHistoryData

    ''' <summary>
    ''' All setup is left to scaleData.init; this structure adds no setup of its own.
    ''' </summary>
    Public Sub init()
        scaleData.init()
    End Sub

    ''' <summary>
    ''' Empties all five lists but leaves the five byte buffers as they are.
    ''' </summary>
    Public Sub Clear()
        scaleData.Female_1_Data.Clear()
        scaleData.Male_1_Data.Clear()
        scaleData.Female_2_Data.Clear()
        scaleData.Male_2_Data.Clear()
        scaleData.Common_Data.Clear()
    End Sub

    ''' <summary>
    ''' A Mixed_Devices value that matches none of the five cases is ignored, so the item is dropped
    ''' without an error.
    ''' </summary>
    Public Sub AddItem(ByVal item As ScaleHistory_Struct, ByVal target_device_list As Mixed_Devices)
        Select Case target_device_list
            Case Mixed_Devices.Female_1
                scaleData.Female_1_Data.Add(item)
            Case Mixed_Devices.Male_1
                scaleData.Male_1_Data.Add(item)
            Case Mixed_Devices.Female_2
                scaleData.Female_2_Data.Add(item)
            Case Mixed_Devices.Male_2
                scaleData.Male_2_Data.Add(item)
            Case Mixed_Devices.Common
                scaleData.Common_Data.Add(item)
        End Select
    End Sub


    ''' <summary>
    ''' item_index must be between 0 and Count - 1.
    ''' </summary>
    Public Sub RemoveItem(ByVal target_device_list As Mixed_Devices, ByVal item_index As Integer)
        ' Later items move down one place, so any index a caller still holds above item_index now
        ' points one item further on. For example, after removing index 1 from three items, the
        ' old index 2 is found at index 1.
        Select Case target_device_list
            Case Mixed_Devices.Female_1
                scaleData.Female_1_Data.RemoveAt(item_index)
            Case Mixed_Devices.Male_1
                scaleData.Male_1_Data.RemoveAt(item_index)
            Case Mixed_Devices.Female_2
                scaleData.Female_2_Data.RemoveAt(item_index)
            Case Mixed_Devices.Male_2
                scaleData.Male_2_Data.RemoveAt(item_index)
            Case Mixed_Devices.Common
                scaleData.Common_Data.RemoveAt(item_index)
        End Select
    End Sub

    ''' <summary>
    ''' Copies only C_V, Unif, Count, S_D and Weight into the caller's item, so any other fields of
    ''' item keep their earlier values. If the chosen list is empty, or the device matches no case,
    ''' item is left unchanged. A list that is not empty still needs an index from 0 to Count - 1.
    ''' </summary>
    Public Sub GetItem(ByVal index As Integer, ByRef item As ScaleHistory_Struct, ByVal src_device_list As Mixed_Devices)
        Select Case src_device_list
            Case Mixed_Devices.Female_1
                If scaleData.Female_1_Data.Count = 0 Then Exit Sub
                item.C_V = scaleData.Female_1_Data(index).C_V
                item.Unif = scaleData.Female_1_Data(index).Unif
                item.Count = scaleData.Female_1_Data(index).Count
                item.S_D = scaleData.Female_1_Data(index).S_D
                item.Weight = scaleData.Female_1_Data(index).Weight
            Case Mixed_Devices.Male_1
                If scaleData.Male_1_Data.Count = 0 Then Exit Sub
                item.C_V = scaleData.Male_1_Data(index).C_V
                item.Unif = scaleData.Male_1_Data(index).Unif
                item.Count = scaleData.Male_1_Data(index).Count
                item.S_D = scaleData.Male_1_Data(index).S_D
                item.Weight = scaleData.Male_1_Data(index).Weight
            Case Mixed_Devices.Female_2
                If scaleData.Female_2_Data.Count = 0 Then Exit Sub
                item.C_V = scaleData.Female_2_Data(index).C_V
                item.Unif = scaleData.Female_2_Data(index).Unif
                item.Count = scaleData.Female_2_Data(index).Count
                item.S_D = scaleData.Female_2_Data(index).S_D
                item.Weight = scaleData.Female_2_Data(index).Weight
            Case Mixed_Devices.Male_2
                If scaleData.Male_2_Data.Count = 0 Then Exit Sub
                item.C_V = scaleData.Male_2_Data(index).C_V
                item.Unif = scaleData.Male_2_Data(index).Unif
                item.Count = scaleData.Male_2_Data(index).Count
                item.S_D = scaleData.Male_2_Data(index).S_D
                item.Weight = scaleData.Male_2_Data(index).Weight
            Case Mixed_Devices.Common
                If scaleData.Common_Data.Count = 0 Then Exit Sub
                item.C_V = scaleData.Common_Data(index).C_V
                item.Unif = scaleData.Common_Data(index).Unif
                item.Count = scaleData.Common_Data(index).Count
                item.S_D = scaleData.Common_Data(index).S_D
                item.Weight = scaleData.Common_Data(index).Weight
        End Select
    End Sub

    Public Function GetNumberOfItemsInList(ByVal requested_list As Mixed_Devices) As Integer
        Select Case requested_list
            Case Mixed_Devices.Female_1
                Return scaleData.Female_1_Data.Count
            Case Mixed_Devices.Male_1
                Return scaleData.Male_1_Data.Count
            Case Mixed_Devices.Female_2
                Return scaleData.Female_2_Data.Count
            Case Mixed_Devices.Male_2
                Return scaleData.Male_2_Data.Count
            Case Mixed_Devices.Common
                Return scaleData.Common_Data.Count
        End Select
        ' Reached only when the device matches none of the cases, so an unknown device reads as an
        ' empty list.
        Return 0
    End Function

    ''' <summary>
    ''' Returns the stored array itself, not a copy, so writes into the result change the stored
    ''' buffer. An unknown device returns Nothing.
    ''' </summary>
    Public Function GetItemBuffer(ByVal target_device_buffer As Mixed_Devices) As Byte()
        Select Case target_device_buffer
            Case Mixed_Devices.Female_1
                Return scaleData.Female_1_Buffer
            Case Mixed_Devices.Male_1
                Return scaleData.Male_1_Buffer
            Case Mixed_Devices.Female_2
                Return scaleData.Female_2_Buffer
            Case Mixed_Devices.Male_2
                Return scaleData.Male_2_Buffer
            Case Mixed_Devices.Common
                Return scaleData.Common_Buffer
            Case Else
                Return Nothing
        End Select
    End Function

    ''' <summary>
    ''' Stores the caller's array reference without copying it, so later changes the caller makes to
    ''' Buffer show up in the stored buffer. An unknown device is ignored.
    ''' </summary>
    Public Sub SetItemBuffer(ByVal target_device_buffer As Mixed_Devices, ByVal Buffer As Byte())
        Select Case target_device_buffer
            Case Mixed_Devices.Female_1
                scaleData.Female_1_Buffer = Buffer
            Case Mixed_Devices.Male_1
                scaleData.Male_1_Buffer = Buffer
            Case Mixed_Devices.Female_2
                scaleData.Female_2_Buffer = Buffer
            Case Mixed_Devices.Male_2
                scaleData.Male_2_Buffer = Buffer
            Case Mixed_Devices.Common
                scaleData.Common_Buffer = Buffer
        End Select
    End Sub

    ''' <summary>
    ''' ReDim without Preserve throws away the old contents and makes a zero-filled array whose
    ''' upper bound is new_size. Its length is therefore new_size + 1; for example, new_size 9 gives
    ''' 10 bytes.
    ''' </summary>
    Public Function InitItemBuffer(ByVal target_device_buffer As Mixed_Devices, ByVal new_size As Integer) As Object
        Select Case target_device_buffer
            Case Mixed_Devices.Female_1
                ReDim scaleData.Female_1_Buffer(new_size)
            Case Mixed_Devices.Male_1
                ReDim scaleData.Male_1_Buffer(new_size)
            Case Mixed_Devices.Female_2
                ReDim scaleData.Female_2_Buffer(new_size)
            Case Mixed_Devices.Male_2
                ReDim scaleData.Male_2_Buffer(new_size)
            Case Mixed_Devices.Common
                ReDim scaleData.Common_Buffer(new_size)
        End Select
        ' The result is always Nothing, so callers get nothing useful from the return value.
        Return Nothing

    End Function

End Structure
