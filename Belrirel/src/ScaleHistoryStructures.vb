' Keeps per-device scale history records and raw byte buffers in value-type containers.
' ScaleMixedHistoryData holds five list/buffer pairs and ScaleSexedHistoryData holds three.
' ScaleSexed_History wraps the latter and routes every add, remove, read, count and buffer call to
' one pair, chosen by its Sexed_Devices argument. init must run before any other call, because
' until then the lists and buffers are Nothing. Records are stored boxed as Object and read back
' through late-bound field access.
Option Explicit On

Structure ScaleMixedHistoryData
    Friend Female_1_Data As List(Of Object)
    Friend Male_1_Data As List(Of Object)
    Friend Female_2_Data As List(Of Object)
    Friend Male_2_Data As List(Of Object)
    Friend Common_Data As List(Of Object)

    Friend Female_1_Buffer As Byte()
    Friend Male_1_Buffer As Byte()
    Friend Female_2_Buffer As Byte()
    Friend Male_2_Buffer As Byte()
    Friend Common_Buffer As Byte()

    ''' <summary>
    ''' Gives every list an empty instance and every buffer a single zero byte, since ReDim x(0)
    ''' allocates one element.
    ''' </summary>
    Public Sub init()
        'data
        Female_1_Data = New List(Of Object)
        Male_1_Data = New List(Of Object)
        Female_2_Data = New List(Of Object)
        Male_2_Data = New List(Of Object)
        Common_Data = New List(Of Object)
        'buffer
        ReDim Female_1_Buffer(0)
        ReDim Male_1_Buffer(0)
        ReDim Female_2_Buffer(0)
        ReDim Male_2_Buffer(0)
        ReDim Common_Buffer(0)
    End Sub
End Structure

Structure ScaleSexedHistoryData
    Friend Scale_1_Data As List(Of Object)
    Friend Scale_2_Data As List(Of Object)
    Friend Common_Data As List(Of Object)

    Friend Scale_1_Buffer As Byte()
    Friend Scale_2_Buffer As Byte()
    Friend Common_Buffer As Byte()

    ''' <summary>
    ''' Calling this again replaces the lists, discarding any items they held.
    ''' </summary>
    Public Sub init()
        'data
        Scale_1_Data = New List(Of Object)
        Scale_2_Data = New List(Of Object)
        Common_Data = New List(Of Object)
        'buffer
        ReDim Scale_1_Buffer(0)
        ReDim Scale_2_Buffer(0)
        ReDim Common_Buffer(0)
    End Sub
End Structure

Structure ScaleSexed_History
    ''' <summary>
    ''' Because this is a structure field, copies of a ScaleSexed_History share the same lists. A
    ''' buffer reassigned on one copy is not seen by the others.
    ''' </summary>
    Private scaleData As ScaleSexedHistoryData

    Public Sub init()
        scaleData.init()
    End Sub

    ''' <summary>
    ''' Empties the lists only; the buffers keep their contents and size.
    ''' </summary>
    Public Sub Clear()
        scaleData.Scale_1_Data.Clear()
        scaleData.Scale_2_Data.Clear()
        scaleData.Common_Data.Clear()
    End Sub

    ''' <summary>
    ''' The structure is boxed into the Object list; a device value that matches no case adds
    ''' nothing.
    ''' </summary>
    Public Sub AddItem(ByVal item As ScaleHistory_Struct, ByVal target_device_list As Sexed_Devices)
        Select Case target_device_list
            Case Sexed_Devices.Scale_1
                scaleData.Scale_1_Data.Add(item)
            Case Sexed_Devices.Scale_2
                scaleData.Scale_2_Data.Add(item)
            Case Sexed_Devices.Common
                scaleData.Common_Data.Add(item)
        End Select
    End Sub

    Public Sub RemoveItem(ByVal target_device_list As Sexed_Devices, ByVal item_index As Integer)
        Select Case target_device_list
            Case Sexed_Devices.Scale_1
                ' An index outside 0 to Count-1 throws ArgumentOutOfRangeException.
                scaleData.Scale_1_Data.RemoveAt(item_index)
            Case Sexed_Devices.Scale_2
                scaleData.Scale_2_Data.RemoveAt(item_index)
            Case Sexed_Devices.Common
                scaleData.Common_Data.RemoveAt(item_index)
        End Select
    End Sub

    Public Sub GetItem(ByVal index As Integer, ByRef item As ScaleHistory_Struct, ByVal src_device_list As Sexed_Devices)
        ' Copies five fields one by one from the boxed record through late binding. A device value
        ' that matches no case leaves item unchanged.
        Select Case src_device_list
            Case Sexed_Devices.Scale_1
                item.C_V = scaleData.Scale_1_Data.Item(index).C_V
                item.Unif = scaleData.Scale_1_Data.Item(index).Unif
                item.Count = scaleData.Scale_1_Data.Item(index).Count
                item.S_D = scaleData.Scale_1_Data.Item(index).S_D
                item.Weight = scaleData.Scale_1_Data.Item(index).Weight

            Case Sexed_Devices.Scale_2
                item.C_V = scaleData.Scale_2_Data.Item(index).C_V
                item.Unif = scaleData.Scale_2_Data.Item(index).Unif
                item.Count = scaleData.Scale_2_Data.Item(index).Count
                item.S_D = scaleData.Scale_2_Data.Item(index).S_D
                item.Weight = scaleData.Scale_2_Data.Item(index).Weight

            Case Sexed_Devices.Common
                item.C_V = scaleData.Common_Data.Item(index).C_V
                item.Unif = scaleData.Common_Data.Item(index).Unif
                item.Count = scaleData.Common_Data.Item(index).Count
                item.S_D = scaleData.Common_Data.Item(index).S_D
                item.Weight = scaleData.Common_Data.Item(index).Weight

        End Select
    End Sub

    Public Function GetNumberOfItemsInList(ByVal requested_list As Sexed_Devices) As Integer
        ' A device value that matches no case falls through and returns 0.
        Select Case requested_list
            Case Sexed_Devices.Scale_1
                Return scaleData.Scale_1_Data.Count
            Case Sexed_Devices.Scale_2
                Return scaleData.Scale_2_Data.Count
            Case Sexed_Devices.Common
                Return scaleData.Common_Data.Count
        End Select
    End Function

    Public Function GetItemBuffer(ByVal target_device_buffer As Sexed_Devices) As Byte()
        ' Returns the stored array itself, so writes by the caller change the held buffer.
        Select Case target_device_buffer
            Case Sexed_Devices.Scale_1
                Return scaleData.Scale_1_Buffer
            Case Sexed_Devices.Scale_2
                Return scaleData.Scale_2_Buffer
            Case Sexed_Devices.Common
                Return scaleData.Common_Buffer
            Case Else
                Return Nothing
        End Select
    End Function

    Public Sub SetItemBuffer(ByVal target_device_buffer As Sexed_Devices, ByVal Buffer As Byte())
        ' Stores the caller's array reference, not a copy.
        Select Case target_device_buffer
            Case Sexed_Devices.Scale_1
                scaleData.Scale_1_Buffer = Buffer
            Case Sexed_Devices.Scale_2
                scaleData.Scale_2_Buffer = Buffer
            Case Sexed_Devices.Common
                scaleData.Common_Buffer = Buffer
        End Select
    End Sub

    ''' <summary>
    ''' ReDim with new_size allocates new_size+1 zeroed bytes, so 10 gives 11. The function declares
    ''' no return type and returns Nothing.
    ''' </summary>
    Public Function InitItemBuffer(ByVal target_device_buffer As Sexed_Devices, ByVal new_size As Integer)
        Select Case target_device_buffer
            Case Sexed_Devices.Scale_1
                ReDim scaleData.Scale_1_Buffer(new_size)
            Case Sexed_Devices.Scale_2
                ReDim scaleData.Scale_2_Buffer(new_size)
            Case Sexed_Devices.Common
                ReDim scaleData.Common_Buffer(new_size)
        End Select
    End Function
End Structure
