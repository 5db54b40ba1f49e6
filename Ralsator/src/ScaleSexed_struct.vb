''' <summary>
''' History lists and raw buffers, one pair per sex and scale, plus the common pair.
''' </summary>
Friend Structure ScaleMixedHistoryData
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
    Sub init()
        Female_1_Data = New List(Of Object)
        Male_1_Data = New List(Of Object)
        Female_2_Data = New List(Of Object)
        Male_2_Data = New List(Of Object)
        Common_Data = New List(Of Object)

        ' Each buffer starts as a one-byte array rather than Nothing.
        ReDim Female_1_Buffer(0)
        ReDim Male_1_Buffer(0)
        ReDim Female_2_Buffer(0)
        ReDim Male_2_Buffer(0)
        ReDim Common_Buffer(0)
    End Sub


End Structure

''' <summary>
''' History lists and raw buffers for scale 1, scale 2 and the combined data.
''' </summary>
Friend Structure ScaleSexedHistoryData
    Friend Scale_1_Data As List(Of Object)
    Friend Scale_2_Data As List(Of Object)
    Friend Common_Data As List(Of Object)
    Friend Scale_1_Buffer As Byte()
    Friend Scale_2_Buffer As Byte()
    Friend Common_Buffer As Byte()
    Sub init()
        Scale_1_Data = New List(Of Object)
        Scale_2_Data = New List(Of Object)
        Common_Data = New List(Of Object)

        ReDim Scale_1_Buffer(0)
        ReDim Scale_2_Buffer(0)
        ReDim Common_Buffer(0)
    End Sub


End Structure
''' <summary>
''' Manages globaly the sexed scale history data 
''' for  3 data collcection in special case that common and sexed 
''' simultenous history display is requested.
''' </summary>
''' <remarks></remarks>
Friend Structure ScaleSexed_History
    ''' <summary>
    ''' This is a structure, so a copy of ScaleSexed_History is a new value, but its Lists and
    ''' buffers are references that the copy shares with the original.
    ''' </summary>
    Private scaleData As ScaleSexedHistoryData
    Sub init()
        Me.scaleData.init()
    End Sub
    ''' <summary>
    '''   Clears the history data collections,
    '''   If user moves to other Breeding list in the program, 
    '''   this Sub is involved to clear the history data
    '''   from the previous batch data collection.
    ''' </summary>
    ''' <remarks></remarks>
    Sub Clear()
        ' Only the lists are emptied; the buffers keep their contents.
        Me.scaleData.Scale_1_Data.Clear()
        Me.scaleData.Scale_2_Data.Clear()
        Me.scaleData.Common_Data.Clear()
    End Sub
    ''' <summary>
    '''   Adds one history record to the history 
    '''   data collections via "Scale_1_Data,Scale_2_Data and Common_Data"
    ''' </summary>
    ''' <remarks></remarks>
    Sub AddItem(ByVal item As ScaleHistory_Struct, ByVal target_device_list As Sexed_Devices)
        ' A Sexed_Devices value not listed here adds nothing.
        Select Case target_device_list
            Case Sexed_Devices.Scale_1_Data
                Me.scaleData.Scale_1_Data.Add(item)
            Case Sexed_Devices.Scale_2_Data
                Me.scaleData.Scale_2_Data.Add(item)
            Case Sexed_Devices.Common_Data
                Me.scaleData.Common_Data.Add(item)
        End Select
    End Sub
    ''' <summary>
    '''   removes one history record  
    '''   from the history data collections via "Scale_1_Data,Scale_2_Data and Common_Data"
    ''' </summary>
    ''' <remarks></remarks>
    Sub RemoveItem(ByVal target_device_list As Sexed_Devices, ByVal item_index As Integer)
        Select Case target_device_list
            Case Sexed_Devices.Scale_1_Data
                Me.scaleData.Scale_1_Data.RemoveAt(item_index)
            Case Sexed_Devices.Scale_2_Data
                Me.scaleData.Scale_2_Data.RemoveAt(item_index)
            Case Sexed_Devices.Common_Data
                Me.scaleData.Common_Data.RemoveAt(item_index)
        End Select
    End Sub
    ''' <summary>
    '''   Gets on element from history data collection  
    '''   "Scale_1_Data,Scale_2_Data or Common_Data" according to target_device_list parameter
    ''' </summary>
    ''' <remarks></remarks>
    Sub GetItem(ByVal index As Integer, ByRef item As ScaleHistory_Struct, ByVal src_device_list As Sexed_Devices)
        ' Items are held as Object, so fields are read late-bound. For a value not listed here,
        ' item is left unchanged.
        Select Case src_device_list
            Case Sexed_Devices.Scale_1_Data
                item.C_V = Me.scaleData.Scale_1_Data.Item(index).C_V
                item.Unif = Me.scaleData.Scale_1_Data.Item(index).Unif
                item.Count = Me.scaleData.Scale_1_Data.Item(index).Count
                item.S_D = Me.scaleData.Scale_1_Data.Item(index).S_D
                item.Weight = Me.scaleData.Scale_1_Data.Item(index).Weight
            Case Sexed_Devices.Scale_2_Data
                item.C_V = Me.scaleData.Scale_2_Data.Item(index).C_V
                item.Unif = Me.scaleData.Scale_2_Data.Item(index).Unif
                item.Count = Me.scaleData.Scale_2_Data.Item(index).Count
                item.S_D = Me.scaleData.Scale_2_Data.Item(index).S_D
                item.Weight = Me.scaleData.Scale_2_Data.Item(index).Weight
            Case Sexed_Devices.Common_Data
                item.C_V = Me.scaleData.Common_Data.Item(index).C_V
                item.Unif = Me.scaleData.Common_Data.Item(index).Unif
                item.Count = Me.scaleData.Common_Data.Item(index).Count
                item.S_D = Me.scaleData.Common_Data.Item(index).S_D
                item.Weight = Me.scaleData.Common_Data.Item(index).Weight
        End Select
    End Sub

    Function GetNumberOfItemsInList(ByVal requested_list As Sexed_Devices) As Integer
        ' A value not listed here returns 0.
        Select Case requested_list
            Case Sexed_Devices.Scale_1_Data
                Return Me.scaleData.Scale_1_Data.Count
            Case Sexed_Devices.Scale_2_Data
                Return Me.scaleData.Scale_2_Data.Count
            Case Sexed_Devices.Common_Data
                Return Me.scaleData.Common_Data.Count
        End Select
    End Function
    ''' <summary>
    '''   Gets buffer of data from device  
    '''   "Scale_1_Data,Scale_2_Data or Common_Data" according to target_device_list parameter
    ''' </summary>
    ''' <remarks></remarks>
    Function GetItemBuffer(ByVal target_device_buffer As Sexed_Devices) As Byte()
        ' A value not listed here returns Nothing.
        Select Case target_device_buffer
            Case Sexed_Devices.Scale_1_Data
                Return Me.scaleData.Scale_1_Buffer
            Case Sexed_Devices.Scale_2_Data
                Return Me.scaleData.Scale_2_Buffer
            Case Sexed_Devices.Common_Data
                Return Me.scaleData.Common_Buffer
        End Select
    End Function
    ''' <summary>
    '''   Sets buffer of data from device  
    '''   "Scale_1_Data,Scale_2_Data or Common_Data" according to target_device_list parameter
    ''' </summary>
    ''' <remarks></remarks>
    Sub SetItemBuffer(ByVal target_device_buffer As Sexed_Devices, ByVal Buffer As Byte())
        ' The given array is stored by reference, not copied, so later changes by the caller show
        ' through.
        Select Case target_device_buffer
            Case Sexed_Devices.Scale_1_Data
                Me.scaleData.Scale_1_Buffer = Buffer
            Case Sexed_Devices.Scale_2_Data
                Me.scaleData.Scale_2_Buffer = Buffer
            Case Sexed_Devices.Common_Data
                Me.scaleData.Common_Buffer = Buffer
        End Select
    End Sub
    ''' <summary>
    '''   Initializes the data buffer size.
    ''' </summary>
    ''' <remarks></remarks>
    Function InitItemBuffer(ByVal target_device_buffer As Sexed_Devices, ByVal new_size As Integer)
        ' ReDim gives new_size + 1 bytes, so 10 gives 11, and the old contents are discarded.
        Select Case target_device_buffer
            Case Sexed_Devices.Scale_1_Data
                ReDim Me.scaleData.Scale_1_Buffer(new_size)
            Case Sexed_Devices.Scale_2_Data
                ReDim Me.scaleData.Scale_2_Buffer(new_size)
            Case Sexed_Devices.Common_Data
                ReDim Me.scaleData.Common_Buffer(new_size)
        End Select
    End Function

End Structure
