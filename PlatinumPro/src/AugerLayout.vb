' Sets up a connection table that links Auger devices, on the input card side, to Silo master
' devices, using table command 215 and showing the masters' maximum device count.
Option Explicit On
Imports DalnoMex
Public Class AugerLayout
    Inherits ConnectDeviceToDeviceTableBaseClass

    Public Sub New()
        m_intTableCommandID = CInt(215)
        m_enumSlaveDeviceCardKind = CARD_KIND.IN
        m_strSlaveDeviceGroupName = "Auger"
        m_listStrMasterDevicesGroups.AddRange(New String() {"Silo"})
        m_boolDisplayMasterMaxDevices = True
    End Sub
    ''' <summary>
    ''' Header texts are set after base initialization from display group names: Auger as input,
    ''' Silo as output, and a device-number label built from two language strings joined by a space.
    ''' </summary>
    Public Overrides Sub InitializeTable(ByVal TablePreferncesSet As Object, Optional ByVal RelatedObjects As List(Of Object) = Nothing)
        MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)

        m_strSlaveDeviceGroupDisplayName = m_objDevicesGroupsManager.GroupNameForDisplay("Auger", TypeOfIO.DI_OR_AI)
        MASTER_DEVICE_COLUMN_HEADER_TEXT = m_objDevicesGroupsManager.GroupNameForDisplay("Silo", TypeOfIO.DO_OR_AO)
        SLAVE_DEVICE_SELECT_COLUMN_HEADER_TEXT = m_strSlaveDeviceGroupDisplayName
        DEVICE_NUMBER_COLUMN_HEADER_TEXT = CStr(Language.Item("PP_Device") & " " & Language.Item("PP_Number"))

    End Sub

End Class
