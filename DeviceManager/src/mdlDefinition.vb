''' <summary>
''' Shared constants and helpers that build DalnoMex.DeviceID values from a raw ID, or from a group,
''' number and IO type.
''' </summary>
Public Module mdlDefinition

    Public NOT_EXIST_IO As Integer = &HFFFF00
    Public NOT_CONNECTED_IO As Integer = 1

    Friend g_ID As DalnoMex.DeviceID
    Public Function DeviceIDParser(DeviceID As Integer) As DalnoMex.DeviceID
        Dim ID As DalnoMex.DeviceID

        ID.DeviceID = DeviceID

        Return ID
    End Function
    Public Function DeviceIDBuilder(DeviceGroupID As Byte, DeviceNumber As Short, DeviceIOType As enumIOType) As DalnoMex.DeviceID

        ' Writes into the module-wide g_ID, so every call shares and overwrites the same stored
        ' value.
        g_ID.GroupID = DeviceGroupID
        g_ID.DeviceNumber = DeviceNumber
        g_ID.IOType = DeviceIOType


        Return g_ID
    End Function

    Public GROUP_NONE As Byte = 0

End Module
