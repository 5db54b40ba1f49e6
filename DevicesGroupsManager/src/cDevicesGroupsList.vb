''' <summary>
''' The groups of one direction in file order, found by GroupID or key name. A lookup of a group
''' not in the list gives Nothing.
''' </summary>
Public Class cDevicesGroupsList
    Implements IEnumerable(Of cDeviceGroup)

    Private m_listGroups As List(Of cDeviceGroup)

    Public Sub New(Groups As List(Of cDeviceGroup))
        m_listGroups = Groups
    End Sub

    Default Public ReadOnly Property Item(GroupID As Short) As cDeviceGroup
        Get
            Return m_listGroups.FirstOrDefault(Function(x) x.GroupID = GroupID)
        End Get
    End Property

    Default Public ReadOnly Property Item(GroupKeyName As String) As cDeviceGroup
        Get
            Return m_listGroups.FirstOrDefault(Function(x) x.KeyName = GroupKeyName)
        End Get
    End Property

    Public Function ContainsGroup(GroupID As Short) As Boolean
        Return Item(GroupID) IsNot Nothing
    End Function

    Public Function ContainsGroup(GroupKeyName As String) As Boolean
        Return Item(GroupKeyName) IsNot Nothing
    End Function

    Public Sub Remove(GroupID As Short)
        m_listGroups.Remove(Item(GroupID))
    End Sub

    ''' <summary>
    ''' Disconnects every device of every group.
    ''' </summary>
    Public Sub ClearGroupsData()
        For Each objGroup In m_listGroups
            objGroup.ClearAll()
        Next
    End Sub

    ''' <summary>
    ''' The number of the connected device at OrderNumber (from 0) in number order, or 0 when the
    ''' group has fewer connected devices.
    ''' </summary>
    Public Function ConnectedDeviceNumber(GroupName As String, Optional OrderNumber As Short = 0) As Short
        Dim listConnected = Item(GroupName).ConnectedDevices
        If OrderNumber < listConnected.Count Then Return listConnected(OrderNumber).DeviceNumber
        Return 0
    End Function

    ''' <summary>
    ''' Enumerates a copy, so a group can be removed inside a For Each over the list.
    ''' </summary>
    Public Function GetEnumerator() As IEnumerator(Of cDeviceGroup) Implements IEnumerable(Of cDeviceGroup).GetEnumerator
        Return m_listGroups.ToList.GetEnumerator
    End Function

    Private Function GetEnumerator1() As IEnumerator Implements IEnumerable.GetEnumerator
        Return GetEnumerator()
    End Function
End Class
