''' <summary>
''' Group description passed to the sub-managers' AddGroup, whose constructor narrows the device
''' count to Short and throws above 32767.
''' </summary>
Public Structure structDeviceGroupAttribute
    Public GroupID As Byte
    Public TotalDevicesInGroup As Short
    Public GroupIOType As enumIOType
    Sub New(GroupID As Byte, TotalDevicesInGroup As Integer, GroupIOType As enumIOType)

        Me.GroupID = GroupID
        Me.TotalDevicesInGroup = TotalDevicesInGroup
        Me.GroupIOType = GroupIOType

    End Sub
End Structure
